Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSVBA
Imports OSStops
Imports OSUtility
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports OSDataStoreAPI
Imports System.IO
Imports System.Security.Permissions

''' <summary>
''' The block is a thin wrapper. Timeframes, symbol, analysis and results housekeeping all go to
''' moStrategy. This class only copies the inner voted signals onto the caller's vote line and
''' logs errors.
''' </summary>
<Serializable()> _
Public MustInherit Class CBlockNSPBase
    Inherits EldeLin.CStrategyBlockBase
    Implements System.Runtime.Serialization.ISerializable, IDisposable

    ''' <summary>
    ''' The inner strategy is owned by this block: it is created in the constructor, recreated
    ''' by LoadSettings and disposed by Dispose.
    ''' </summary>
    Protected moStrategy As CStrategyBlockBase

    ''' <summary>
    ''' This is Friend, so only code in this assembly can ask a block to compile.
    ''' </summary>
    Friend MustOverride Function CompileStrategy() As Boolean

    Protected Sub New()
        ' This is the full name of the runtime type, namespace included, so every instance of
        ' the same derived block carries the same unique ID.
        Me.msUniqueID = Me.GetType.ToString
        Me.mbDirty = True
        Me.moStrategy = New CStrategyMain
    End Sub

    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)

        ' The default constructor runs first, so a deserialized block gets a new CStrategyMain
        ' and the type-name ID exactly as a new one does. Only the settings date differs: it
        ' is set to the moment of deserialization.
        Me.New()

        mbDirty = True
        mdSettingsDate = Now

    End Sub

    ''' <summary>
    ''' Nothing is written to the stream, and the deserialization constructor reads nothing
    ''' back. Anything added here has to be read back there as well.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
    End Sub

    Public Overrides Function LongDescription() As String

        Dim sRet As String = String.Empty

        ' An exception filter runs before the stack unwinds, which is why
        ' Marshal.GetExceptionPointers is called inside the When clause, where it still sees
        ' the live exception. FilterNativeException is given sRet for native details that are
        ' appended to the log. An exception the filter rejects is not caught here and reaches
        ' the caller. The same pattern guards every member below.
        Try
            LongDescription = "Signal generator for Dalriza Systems Proprietary block."
        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Function

    Public Overrides ReadOnly Property Symbol() As String
        '  The Symbol for this block
        '  NOTE:  This must be ThreadSafe and cheap!!

        Get

            Dim sRet As String = String.Empty

            Try
                If moStrategy Is Nothing Then
                    ' An empty string is returned when there is no inner strategy, for example
                    ' after Dispose. A logged exception instead falls through and returns
                    ' Nothing.
                    Return ""
                End If
                Return moStrategy.Symbol
            Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
                LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
            End Try

        End Get

    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer

        Get

            Dim sRet As String = String.Empty

            Try
                ' There is no Nothing check here. moStrategy is set by every constructor and
                ' cleared only by Dispose, so this must not be read after Dispose. After a
                ' logged exception the getter returns 0.
                Return moStrategy.Timeframe
            Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
                LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
            End Try

        End Get

    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        '  True if block can accept multiple connections of the same type
        '  NOTE:  This must be ThreadSafe and cheap!!

        Get

            Dim sRet As String = String.Empty

            Try
                AcceptsMultipleConnections = False
            Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
                LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
            End Try

        End Get

    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        '  True if block has otTracks for voting
        '  NOTE:  This must be ThreadSafe and cheap!!

        Get

            Dim sRet As String = String.Empty

            Try
                ' This is False: nothing in this class produces track signals. The same holds
                ' for filter lists in HasFilters.
                HasTracks = False
            Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
                LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
            End Try

        End Get

    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        '  True if block has vote line
        '  NOTE:  This must be ThreadSafe and cheap!!

        Get

            Dim sRet As String = String.Empty

            Try
                ' This is True because Analyze writes the vote line into oSignals.
                HasVote = True
            Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
                LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
            End Try

        End Get

    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        '  True if block has filter list for voting
        '  NOTE:  This must be ThreadSafe and cheap!!

        Get

            Dim sRet As String = String.Empty

            Try
                HasFilters = False
            Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
                LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
            End Try

        End Get

    End Property

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        ' Cat 2162 : Calls the new overloaded LoadSettings to be able to handle both File and Database SBP.
        '  Load strategy settings if needed

        '  NOTE:  This function will be called in a MultiThreaded environment 
        '    any global data MUST be initialized by the call to InstanceMain from
        '    the parent before the child threads are initialized
        '  NOTE:  This function MUST be thread safe!!

        Dim sRet As String = String.Empty

        Try
            ' Dispose clears moStrategy. Recreating it here lets a disposed block load
            ' settings again. It also gives a new inner strategy to Timeframe, SetTimeFrames
            ' and Analyze, which do not check for Nothing.
            If moStrategy Is Nothing Then
                'Instance moStrategy if it's nothing
                moStrategy = New CStrategyMain
            End If

            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        '  Save strategy settings if needed

        '  NOTE:  This function will be called in a MultiThreaded environment 
        '    any global data MUST be initialized by the call to InstanceMain from
        '    the parent before the child threads are initialized
        '  NOTE:  This function MUST be thread safe!!

        Dim sRet As String = String.Empty

        Try

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        '  Delete all strategy data regarding this block
        '  Qt2491 - added sPath to the list of inputs

        '  NOTE:  This must be ThreadSafe

        Dim sRet As String = String.Empty

        Try

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        '  This Function is called after the block has been connected to a CNSdp.
        '  The block must verify the timeframes it expects to process and compare to those available from the nNumPCs and anPeriodicity argument and
        '  if necessary reduce or eliminate processing of unneeded timeframes.  anPeriodicity is an array of offsets of enuCompression, with the
        '  index of the array being the index of the primary period to process, for example anPeriodicity(0) .. anPeriodicity(nNumPeriodicities-1) should
        '  be processed as anPeriodicity(nIndex) where lper is 0 or lPeriodicities -1.

        Dim sRet As String = String.Empty

        ' The arrays are passed ByRef, so if the inner strategy replaces or trims them, the
        ' caller sees the change.
        Try
            ' CHG20120926 reinstated code
            moStrategy.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
        '  Enter with a collection.  The block should put it's externally accessible parameters into the collection.
        '  NOTE:  This function MUST be thread safe!!

        Dim sRet As String = String.Empty

        Try

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)

        Dim sRet As String = String.Empty

        Try

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        '  Allows another block or the base class to ask that references to blocks used by this block as inputs be changed
        '  by this block.  Base strategy is included so  a compiled block within the strategy can be used in other blocks.
        '
        '  NOTE:  This function MUST be thread safe!!

        Dim sRet As String = String.Empty

        Try

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As EldeLin.INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As EldeLin.INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        ' Plot the VotingSignals for this block.  Expects DP range to be set.

        '  NOTE:  This function MUST be thread safe!!

        Dim sRet As String = String.Empty

        Try

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        '  Do some action based on a right double click.  nButton and nShift are defined the same as under the MSForms convention - nButton = 1 = left button, 2=Right button, 3 = both
        '  nShift is 1 for shift key down, 2 for ctrl, 3 for alt.
        '  In addition to the base functionality, blocks can then launch a form, go to some additional time periods, etc.

        '  NOTE:  This function must be ThreadSafe - specifically it should never reference the persistent moParams variable of the current block.

        Dim sRet As String = String.Empty

        Try
            If nButton = 1 And nShift = 0 Then     '  the left button - may want to plot or get detail
            End If    '  END nButton=1 and nShift = 0

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal bSystem As Boolean, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
        '  To be used for optimization.  BLOCK is called as the user right double clicks
        '  an to find the scores and parameters at that voting PlotLine.  The block should
        '  always search backwards to get to the voting signal on the row clicked.  otTrack
        '  signals and scores are used for optimization, Voting signals/scores for display.
        '  Forward is to be set to False.  Result can be sResults or 
        '  otTrack.
        '
        '  NOTE:  This function MUST be thread safe!!

        Dim sRet As String = String.Empty

        Try
            ' The result is always Nothing and bValidParams is left as the caller set it, so
            ' callers must not index the returned array.
            GetParametersOfRightClickedItem = Nothing

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Function

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal sName As String, ByVal nType As EldeLin.enuTrackType)
        '  Do something special when a otTrack signal is double clicked.
        '  nButton and nShift are defined the same as under the MSForms convention - nButton = 1 = left button, 2=Right button, 3 = both
        '  nShift is 1 for shift key down, 2 for ctrl, 3 for alt.
        '  In addition to the base functionality, blocks can then launch a form, go to some additional time periods, etc.

        '  NOTE:  This function must be ThreadSafe - specifically it should never reference the persistent moParams variable of the current block.
        '

        Dim sRet As String = String.Empty

        Try
        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As EldeLin.CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        '  Lets the wrapped strategy do the analysis, then copies its voted signals
        '  onto the vote line of oSignals.

        Dim sRet As String = String.Empty

        Dim moSignals As CVotingSignalsBase
        Dim nNumVoteSignals As Integer
        Dim anVoteRec() As Integer
        Dim anVoteSignal() As Integer
        Dim anVoteScoreLong() As Short
        Dim anVoteScoreShort() As Short

        Try

            ' moSignals starts as Nothing and is set only through the ByRef argument of the
            ' inner Analyze. oSignals itself is never handed to the inner strategy.
            ' anScoreLong and anScoreShort pass through ByRef, so scores the inner strategy
            ' writes reach the caller directly.
            moStrategy.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, moSignals, anScoreLong, anScoreShort)
            ' The cast requires the inner signals object to be a CVoteLineBase; any other type
            ' throws InvalidCastException, and Nothing fails on the call. The vote arrays are
            ' passed in unsized and then handed to SetVoteLine. The Nothing argument sits in
            ' the same position in both calls, so the two argument lists must change together.
            nNumVoteSignals = DirectCast(moSignals, CVoteLineBase).VotedSignals(nPeriodicity, nCompression, anVoteRec, anVoteSignal, Nothing, anVoteScoreLong, anVoteScoreShort)
            ' The record count is oDP.NumRec, the whole data range, not nNumRec, so the vote
            ' line spans every record. For example, with 1,000 records, nStartRec 900 and
            ' nNumRec 100, the line is still sized for 1,000 records.
            oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, nNumVoteSignals, anVoteRec, anVoteSignal, Nothing, anVoteScoreLong, anVoteScoreShort)

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Dim sRet As String = String.Empty

        Try
            ' The DirectCast requires the inner strategy to implement IDisposable; otherwise
            ' InvalidCastException is thrown before moStrategy is cleared.
            If Not moStrategy Is Nothing Then
                DirectCast(moStrategy, IDisposable).Dispose()
            End If
            ' Once cleared, a second Dispose does nothing, and the guarded results
            ' housekeeping members become no-ops until LoadSettings creates a new inner
            ' strategy.
            moStrategy = Nothing
        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    'Cat 2162 : Method for compiling NSP Block. Will remain the same for Flat file and SBP

    Protected Function CompileNSPBlock(ByVal sBlockFileName As String) As Boolean
        'calls VBA compile for the block file

        Dim sMessage As String

        ' This member has no Try/Catch, so exceptions from Compile reach the caller. It
        ' returns False only when Compile reports failure. The log line names the block file.
        If Not CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileStrategies, sBlockFileName, False, False, False, False, SettingsDate, sMessage) Then
            'Log error message
            Log(TL("Compile errors in strategy: '%1'", sBlockFileName))
            Return False
        End If

        Return True

    End Function

    Public Overrides Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType)
        ' Deletes results for the currently selected symbol

        Dim sRet As String = String.Empty

        Try

            ' This Nothing guard and the matching ones below make results housekeeping a
            ' silent no-op after Dispose.
            If Not moStrategy Is Nothing Then
                moStrategy.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
            End If
        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub DeleteResultsNotInFL(sProfilePath As String)
        'Deletes results not in the Filter list
        Dim sRet As String = String.Empty
        Try
            If Not moStrategy Is Nothing Then
                moStrategy.DeleteResultsNotInFL(sProfilePath)
            End If
        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try
    End Sub

    Public Overrides Sub DeleteResultsByFilter(sProfilePath As String, sOmniDataDBPath As String, ByVal sKeepFilter As String, bStaticList As Boolean)
        'Deletes results In the Filter list
        Dim sRet As String = String.Empty
        Try
            If Not moStrategy Is Nothing Then
                moStrategy.DeleteResultsByFilter(sProfilePath, sOmniDataDBPath, sKeepFilter, bStaticList)
            End If
        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try
    End Sub

    Public Overrides Sub ReleaseResultsDatabase()

        Dim sRet As String = String.Empty

        Try
            If Not moStrategy Is Nothing Then
                moStrategy.ReleaseResultsDatabase()
            End If

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub AcquireResultsDatabase(sResultsDB As String)

        Dim sRet As String = String.Empty

        Try
            If Not moStrategy Is Nothing Then
                moStrategy.AcquireResultsDatabase(sResultsDB)
            End If

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

    Public Overrides Sub ResetCache()
        'Fixes an issue with Optimization when using NSP blocks

        Dim sRet As String = String.Empty

        Try
            If Not moStrategy Is Nothing Then
                moStrategy.ResetCache()
            End If

        Catch oExcep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sRet)
            LogError(oExcep, Err.Number, Err.Description, oExcep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sRet, False)
        End Try

    End Sub

End Class
