' Combines a voting block and an ARM2R3 block into one strategy block, so that a single block both
' votes arrays of signals and then filters them. Nearly every call is forwarded to the voting
' block first and the ARM2R3 block second, on the same arguments, and a signals object written by
' the vote is then read by the filter. The two inner blocks share one tolerance and one UniqueID.
' SynchronizeVoteProperties copies the tolerance from voting to ARM2R3 and forces the "any" vote
' method; it runs after construction, deserialization, loading, saving and an accepted edit
' dialog. Both Analyze and the edit dialog require ARM2 authorization.
Imports EldeLin
Imports OSDataStoreAPI
Imports OSUtility
Imports System.Runtime.Serialization

''' <summary>
''' Only the two inner blocks are serialized under fixed keys; everything the combined block reports
''' is read from them, apart from the fixed name, descriptions, symbol and timeframe.
''' </summary>
<Serializable()> Public Class CBlockClassicARM2R3Voting
    Inherits CStrategyBlockBase
    Implements System.IDisposable
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Always holds a CBlockVoting, because the constructors, SynchronizeVoteProperties,
    ''' EditSettingsEx and DoVoteProbe cast it with DirectCast, which throws for any other type.
    ''' </summary>
    Private moVote As CStrategyBlockBase
    ''' <summary>
    ''' Always holds a CBlockARM2R3, cast the same way as moVote; its tolerance follows the voting
    ''' block's tolerance.
    ''' </summary>
    Private moARM2R3 As CStrategyBlockBase

    ''' <summary>
    ''' A new block owns a new voting block and a new ARM2R3 block, synchronised as on loading.
    ''' </summary>
    Public Sub New()
        moVote = New CBlockVoting()
        moARM2R3 = New CBlockARM2R3()
        SynchronizeVoteProperties()
    End Sub

    ''' <summary>
    ''' Deserialization constructor; the keys and types read here must match those written by
    ''' GetObjectData, or GetValue throws. The sync afterwards reapplies the shared tolerance and
    ''' the vote method to the restored blocks.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        moVote = CType(oData.GetValue("moVote", GetType(CBlockVoting)), CBlockVoting)
        moARM2R3 = CType(oData.GetValue("moARM2R3", GetType(CBlockARM2R3)), CBlockARM2R3)
        SynchronizeVoteProperties()
    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, _
    SerializationFormatter:=True)> Protected Sub GetObjectData(ByVal oData As SerializationInfo, _
                                                                        ByVal oContext As StreamingContext) _
                                                                        Implements ISerializable.GetObjectData
        ' Each inner block is serialized as its own object graph, so its settings travel with it.
        oData.AddValue("moVote", moVote, GetType(CBlockVoting))
        oData.AddValue("moARM2R3", moARM2R3, GetType(CBlockARM2R3))
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim sSource As String = String.Empty
        Try
            ' Voting is disposed before ARM2R3; if its Dispose throws an exception the filter
            ' accepts, the ARM2R3 block is not disposed, because the catch sits outside both
            ' calls.
            If TypeOf moVote Is IDisposable Then DirectCast(moVote, IDisposable).Dispose()
            If TypeOf moARM2R3 Is IDisposable Then DirectCast(moARM2R3, IDisposable).Dispose()
        Catch oEx As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            ' sSource starts empty and is handed to the filter; whatever it holds afterwards is
            ' appended to the stack trace in the log. Exceptions the filter rejects are not caught
            ' here and reach the caller.
            modOTError.LogError(oEx, Err.Number, Err.Description, String.Concat(oEx.StackTrace, vbCrLf, vbCrLf, "NATIVE EXCEPTION INFO/STACK:", vbCrLf, sSource), False)
        End Try
    End Sub

    ''' <summary>
    ''' The same catch-and-log pattern is used in every member; when a function or getter logs an
    ''' exception, it falls off its end and returns the type's default value (Nothing, False, 0).
    ''' </summary>
    Public Overrides Function Name() As String
        Dim sSource As String = String.Empty
        Try
            Return "ARM2R3"
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' The getter returns this block's own field; the setter also writes the same value into both
    ''' inner blocks, so all three carry one ID.
    ''' </summary>
    Public Overrides Property UniqueID() As String
        Get
            Dim sSource As String = String.Empty
            Try
                Return msUniqueID
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal value As String)
            msUniqueID = value
            moVote.UniqueID = value
            moARM2R3.UniqueID = value
        End Set
    End Property

    ''' <summary>
    ''' Text goes through TL before it is returned, as it does for every message and title shown by
    ''' this class.
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sSource As String = String.Empty
        Try
            Return TL("ARM2 Release 3 Voting")
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    Public Overrides Function LongDescription() As String
        Dim sSource As String = String.Empty
        Try
            Return TL("Vote arrays of signals and generates a voteline. Then filter the signals using the ARM2 Release 3 Neural Networks.")
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' The symbol is fixed and does not depend on either inner block.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sSource As String = String.Empty
            Try
                Return ""
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The timeframe is fixed at 0 and is not taken from either inner block.
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sSource As String = String.Empty
            Try
                Return 0
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Taken from the voting block alone, because that block is the one that receives the connected
    ''' signals.
    ''' </summary>
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sSource As String = String.Empty
            Try
                Return moVote.AcceptsMultipleConnections
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The non-short-circuit Or reads both inner blocks every time and is True when either one has
    ''' tracks.
    ''' </summary>
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sSource As String = String.Empty
            Try
                Return moVote.HasTracks Or moARM2R3.HasTracks
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sSource As String = String.Empty
            Try
                Return moVote.HasVote Or moARM2R3.HasVote
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sSource As String = String.Empty
            Try
                Return moVote.HasFilters Or moARM2R3.HasFilters
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The combined block counts as changed when either inner block is changed, so an edit to the
    ''' filter alone still reports the block as dirty.
    ''' </summary>
    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Dim sSource As String = String.Empty
            Try
                Return moVote.Dirty Or moARM2R3.Dirty
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SettingsDate() As Date
        Get
            Dim sSource As String = String.Empty
            Try
                ' Takes the later of the two settings dates by comparing their OLE Automation
                ' values; for example, values of 10.5 and 12.25 give 12.25, the ARM2R3 block's
                ' date.
                Return Date.FromOADate(Math.Max(moVote.SettingsDate.ToOADate, moARM2R3.SettingsDate.ToOADate))
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Loads through the full overload without a DAO database or OleDb connection, passing Nothing
    ''' for both.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sSource As String = String.Empty
        Try
            Call LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sSource As String = String.Empty
        Try
            ' Voting loads first; both blocks read from the same strategy, profile and results
            ' paths.
            Call moVote.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
            Call moARM2R3.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
            ' Loading may replace the voting block's tolerance and vote method, so the sync runs
            ' afterwards to restore the "any" method and give ARM2R3 the loaded tolerance.
            Call SynchronizeVoteProperties()
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sSource As String = String.Empty
        Try
            ' Both blocks save to the same path; the sync afterwards keeps the in-memory pair
            ' consistent after the save.
            Call moVote.SaveSettings(sPath, bReSave)
            Call moARM2R3.SaveSettings(sPath, bReSave)
            Call SynchronizeVoteProperties()
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the invariants that the two blocks depend on. Each caller runs it after any step that
    ''' can change the voting block's settings.
    ''' </summary>
    Private Sub SynchronizeVoteProperties()
        Dim oARM2R3 As CBlockARM2R3 = DirectCast(moARM2R3, CBlockARM2R3)
        Dim oVote As CBlockVoting = DirectCast(moVote, CBlockVoting)

        ' The tolerance is copied from voting to ARM2R3 only, never back, so a tolerance set
        ' directly on the ARM2R3 block is overwritten at the next sync.
        oARM2R3.Tolerance = oVote.Tolerance

        'We need the any vote with classic ARM2
        oVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAny
    End Sub

    ''' <summary>
    ''' Deletes both blocks' settings from the same path, voting first.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sSource As String = String.Empty
        Try
            Call moVote.DeleteSettings(sPath)
            Call moARM2R3.DeleteSettings(sPath)
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog is opened with no parameter delegate, so the Strategy Wizard refusal further down
    ''' is never reached through this overload; delAddBlock is not passed on.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sSource As String = String.Empty
        Try
            Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sSource As String = String.Empty

        Try
            Dim oFrm As frmBlockClassicARM2R3Voting
            Dim oVote As CBlockVoting = DirectCast(moVote, CBlockVoting)
            Dim oARM2R3 As CBlockARM2R3 = DirectCast(moARM2R3, CBlockARM2R3)

            ' The user needs authorization for at least one of the three ARM2 kinds (stocks,
            ' futures or funds); otherwise the dialog is not shown and False is returned.
            If Not (goSecurity.AuthorizedARM2Stocks Or goSecurity.AuthorizedARM2Futures Or goSecurity.AuthorizedARM2Funds) Then
                MsgBox(TL("You're not authorized to use ARM2."), MsgBoxStyle.Exclamation, "Not Authorized")
                Return False
            End If

            ' Any parameter delegate means the call comes from a Strategy Wizard experiment; the
            ' block offers no parameters there, in line with GetParameterList adding nothing, so
            ' the call is refused.
            If delAddParam IsNot Nothing Then
                MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), _
                       MsgBoxStyle.Information, TL("Strategy Wizard"))
                Return False
            End If
            oFrm = New frmBlockClassicARM2R3Voting()
            ' The dialog gets this block's read-only flag before the inner blocks fill its two
            ' controls.
            oFrm.BlockReadOnly = BlockReadOnly
            ' Each inner block fills its own control on the shared form; the ARM2R3 control also
            ' receives the strategy path.
            oVote.InitUI(oFrm.ctlBlockVoting1, False, False, True, Nothing)
            oARM2R3.InitUI(oFrm.ctlBlockARM2R31, sPath)
            ' Values are read back only when the dialog closes with OK; any other result leaves
            ' both blocks unchanged and returns False.
            Dim bOK As Boolean = oFrm.ShowDialog = Windows.Forms.DialogResult.OK
            If bOK Then
                ' The sync after reading the values passes a tolerance edited in the dialog on to
                ' the ARM2R3 block at once.
                oVote.GetValuesFromUI(oFrm.ctlBlockVoting1)
                oARM2R3.GetValuesFromUI(oFrm.ctlBlockARM2R31)
                Call SynchronizeVoteProperties()
            End If
            ' The ARM2R3 control is terminated explicitly before the form is disposed, whether or
            ' not OK was chosen.
            oFrm.ctlBlockARM2R31.Terminate()
            oFrm.Dispose()
            Return bOK
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim sSource As String = String.Empty
        Try
            ' Both blocks receive the same timeframe arrays by reference, voting first, so any
            ' change voting makes to them is what ARM2R3 sees.
            Call moVote.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
            Call moARM2R3.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds nothing to colList; the block exposes no parameters of its own.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
        Dim sSource As String = String.Empty
        Try
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Makes no change to either inner block, whatever colList holds.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
        Dim sSource As String = String.Empty
        Try
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, vbCrLf, vbCrLf, "NATIVE EXCEPTION INFO/STACK:", vbCrLf, sSource), False)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves both inner blocks unchanged for every argument.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sSource As String = String.Empty
        Try
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, vbCrLf, vbCrLf, "NATIVE EXCEPTION INFO/STACK:", vbCrLf, sSource), False)
        End Try
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sSource As String = String.Empty
        Try
            ' Both blocks draw into the same plot with the same range of records, voting first, so
            ' the filter's output is drawn over the vote.
            moVote.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
            moARM2R3.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim sSource As String = String.Empty
        Try
            ' A left click (button 1) with no shift key opens the voting assistant, and button 1
            ' with shift 1 opens the combined probe; any other button and shift combination does
            ' nothing.
            If nButton = 1 And nShift = 0 Then
                Call DoAssistant(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, nPeriodicity, nCompression, lRec, sStrategyPath)
            ElseIf nButton = 1 And nShift = 1 Then
                Call DoVoteProbe(oSignals, tSettings.dBTEndDate, oDP, lRec, oSymbol)
            End If
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        Dim sSource As String = String.Empty
        Try
            ' Track clicks go to the voting block alone; the ARM2R3 block is never given them.
            Call moVote.ClickTrack(nButton, nShift, sUniqueID, oDP, oResult, oSignals, nPeriodicity, nCompression, tSettings, sName, nType)
        Catch oEX As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim sSource As String = String.Empty
        Try
            ' Checked per symbol type of the data; without authorization the method returns with
            ' neither block run and the signals and score arrays left as they came in.
            If Not goSecurity.AuthorizedARM2(oDP.SymbolType) Then Return

            ' Voting must run first: it fills oSignals and the score arrays, and the ARM2R3 call
            ' that follows receives them by reference to filter the voted signals.
            Call moVote.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
            Call moARM2R3.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
        Catch oEx As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(oEx, Err.Number, Err.Description, String.Concat(oEx.StackTrace, vbCrLf, vbCrLf, "NATIVE EXCEPTION INFO/STACK:", vbCrLf, sSource), False)
        End Try
    End Sub

    Private Sub DoAssistant(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        ' The assistant is the voting block's own click handling; no symbol is passed to it.
        Call moVote.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, Nothing, nPeriodicity, nCompression, lRec, sStrategyPath)
    End Sub

    Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal oSymbol As INSSymbol)
        ' Only records 0 through NumRec - 1 are probed; with NumRec = 100, nRec = 100 or -1
        ' returns before any form is created.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then Exit Sub
        Dim oVoteProbe As ctlBlockVotingProbe
        Dim oARM2Probe As ctlBlockARM2R3Probe
        Dim VoteDir As enuSigSign
        ' The form is built from the two probe variables before either setup call runs.
        Dim oFrm As New frmBlockClassicARM2R3Probe(oVoteProbe, oARM2Probe)
        Dim oVote As CBlockVoting = DirectCast(moVote, CBlockVoting)
        Dim oARM2R3 As CBlockARM2R3 = DirectCast(moARM2R3, CBlockARM2R3)

        ' The voting probe is set up before the ARM2R3 probe, for the same record, and VoteDir is
        ' then passed on to the ARM2R3 setup.
        Call oVote.SetupVoteProbe(oVoteProbe, oSignals, oDP, nRec, VoteDir)
        Call oARM2R3.SetupVoteProbe(oARM2Probe, oSignals, dBTEndDate, oDP, nRec, oSymbol, VoteDir)

        ' The probe is modal, and the form is disposed once it closes.
        Call oFrm.ShowDialog()
        oFrm.Dispose()
    End Sub

End Class
